#!/bin/bash
# Builds and starts the program: Xvfb when there is no display, a CUPS PDF printer, MONO_IOMAP=all.
set -e
cd "$(dirname "$0")"
dotnet build src -nologo -v q
if command -v cupsd >/dev/null && ! lpstat -p PDF >/dev/null 2>&1; then
  cupsd && sleep 1 && lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd && lpadmin -d PDF
fi
export MONO_IOMAP=all
cd src/bin/Debug/net48
if [ -z "$DISPLAY" ]; then exec xvfb-run -a -s "-screen 0 1280x1024x24" mono SQLServerPrint2005.exe; fi
exec mono SQLServerPrint2005.exe

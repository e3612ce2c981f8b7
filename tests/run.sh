#!/bin/bash
# Builds everything and runs the tests (xunit under Mono, with Xvfb for the forms and a CUPS PDF printer).
# Each test class runs in a process of its own, on the shipped config files, as the program starts.
set -e
cd "$(dirname "$0")/.."
dotnet build tests/SQLServerPrint2005.Tests -nologo -v q -clp:ErrorsOnly
if command -v cupsd >/dev/null && ! lpstat -p PDF >/dev/null 2>&1; then
  cupsd && sleep 1 && lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd && lpadmin -d PDF
fi
export MONO_IOMAP=all
out=tests/SQLServerPrint2005.Tests/bin/Debug/net48
status=0
: > /tmp/xunit.log
for class in $(sed -n 's/^Public Class \([A-Za-z]*Tests\)$/\1/p' tests/SQLServerPrint2005.Tests/*.vb); do
  cp src/config/*.xml $out/config/
  timeout 600 xvfb-run -a -s "-screen 0 1280x1024x24" mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
    $out/SQLServerPrint2005.Tests.dll -noshadow -parallel none -class SQLServerPrint2005.Tests.$class "$@" 2>&1 | tee -a /tmp/xunit.log
  [ "${PIPESTATUS[0]}" = 0 ] || status=1
done
cp src/config/*.xml $out/config/
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/xunit.log |
  awk '{t+=$1-$2-$3-$4; f+=$2+$3} END {print "tests: " t " passed, " f " failed"}'
exit $status

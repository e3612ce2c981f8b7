#!/bin/bash
# Builds everything and runs the tests (xunit under Mono, with Xvfb for the forms).
set -e
cd "$(dirname "$0")/.."
dotnet build tests/SQLServerPrint2005.Tests -nologo -v q -clp:ErrorsOnly
export MONO_IOMAP=all
set +e
xvfb-run -a -s "-screen 0 1280x1024x24" mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  tests/SQLServerPrint2005.Tests/bin/Debug/net48/SQLServerPrint2005.Tests.dll -noshadow -parallel none "$@" | tee /tmp/xunit.log
status=${PIPESTATUS[0]}
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/xunit.log | awk '{print "tests: " $1-$2-$3-$4 " passed, " $2+$3 " failed"}'
exit $status

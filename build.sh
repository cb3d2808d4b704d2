#!/bin/sh
# Builds the whole suite into bin/ and runs the tests under Mono (needs a display: Xvfb, see README).
set -e
cd "$(dirname "$0")"
dotnet build SimpleDNS.slnx -nologo -v q "$@"
export MONO_IOMAP=all MONO_EVENTLOG_TYPE="local:$PWD/bin/eventlog"
mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Tests.dll -noshadow -parallel none

#!/usr/bin/env bash
# Builds every project (controls, stand-ins, examples, tests) and runs all tests under Mono.
# Where no DISPLAY is set, it runs itself again under Xvfb.
set -eu
cd "$(dirname "$0")"
[ -n "${DISPLAY:-}" ] || exec xvfb-run -a -s "-screen 0 1024x768x24" bash "$0" "$@"
export MONO_IOMAP=all
projects="001_FenmelixGroupChartBar/example 001_FenmelixGroupChartBar/tests 002_PrinelixNeedleGauge/example 002_PrinelixNeedleGauge/tests"
for p in $projects; do dotnet build "$p" -nologo -v quiet; done
runner=$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
# The tests get a registry of their own (Mono keeps it under $HOME/.mono/registry), so that they
# leave the user's own trial record alone.
home=$(mktemp -d)
trap 'rm -rf "$home"' EXIT
status=0
for dll in 001_FenmelixGroupChartBar/tests/bin/Debug/net48/FenmelixGroupChartBar.Tests.dll 002_PrinelixNeedleGauge/tests/bin/Debug/net48/NeedleGauge.Tests.dll; do
  HOME=$home mono "$runner" "$dll" -parallel none || status=1
done
exit $status

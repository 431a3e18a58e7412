#!/usr/bin/env bash
# Builds everything and runs all tests (see README.md). Installs what a new machine lacks.
set -euo pipefail
cd "$(dirname "$0")"
missing=()
command -v mono >/dev/null || missing+=(mono-complete)
command -v xvfb-run >/dev/null || missing+=(xvfb)
command -v xauth >/dev/null || missing+=(xauth)
if [ ${#missing[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${missing[@]}" >/dev/null
fi
dotnet build ZaldaTix.slnx -nologo -v q -clp:ErrorsOnly
export MONO_IOMAP=all
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
status=0
for t in tests/CSharp/bin/Debug/ZaldaTix.Tests.CSharp.dll tests/VB/bin/Debug/ZaldaTix.Tests.VB.dll; do
  xvfb-run -a mono "$runner" "$t" -noappdomain -parallel none || status=1
done
# The Clarity parts are net8.0: their tests (net10.0) run on .NET with the same runner's .NET build.
DOTNET_ROLL_FORWARD=Major dotnet "${runner%/net48/*}/net6.0/xunit.console.dll" tests/Clarity/bin/Debug/ZaldaTix.Tests.Clarity.dll -parallel none || status=1
exit $status

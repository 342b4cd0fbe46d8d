#!/bin/bash
# Builds everything and runs the tests: installs what a clean machine lacks (Mono, Xvfb,
# PostgreSQL, xdotool), starts the SQL Server stand-in, runs xunit under Xvfb.
set -e
cd "$(dirname "$0")/.."
need=""
for p in mono-complete xvfb xauth xdotool postgresql; do dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"; done
if [ -n "$need" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build stubs/SqlServer/SqlServerStandIn.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build tests/MotifScore.Tests.vbproj -nologo -v q -clp:ErrorsOnly
export MONO_IOMAP=all PATH="$PWD/stubs/SqlServer/tools:$PATH"
stubs/SqlServer/start.sh
cp -r "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/." tests/bin/Debug/
cd tests/bin/Debug
xvfb-run -a -s "-screen 0 1280x1024x24" mono xunit.console.exe MotifScore.Tests.dll -noappdomain -parallel none -noshadow "$@"

#!/usr/bin/env bash
# Builds everything and runs the tests (xunit 2 console runner under mono and xvfb-run), with the
# stand-in database up and Mono's registry in a new $HOME.
set -e
cd "$(dirname "$0")/.."
bash stubs/baza_start.sh
dotnet build tests/JKFiskalizatorPOSNET.Tests.vbproj -c Release -v q -nologo
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export HOME=$(mktemp -d)
xvfb-run -a mono "$runner" tests/bin/Release/net48/JKFiskalizatorPOSNET.Tests.dll -noappdomain -parallel none

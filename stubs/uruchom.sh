#!/usr/bin/env bash
# Starts the program against the STAND-INS of stubs/: the stand-in database up (its data reset),
# the registry settings of stubs/ustawienia.xml in Mono's registry, the program built and running
# (under xvfb-run when there is no display). Receipts go to the port file named in the settings.
set -e
cd "$(dirname "$0")/.."
bash stubs/baza_start.sh
klucz="$HOME/.mono/registry/CurrentUser/software/jk_fiskalizator_posnet"
mkdir -p "$klucz" && cp stubs/ustawienia.xml "$klucz/values.xml"
dotnet build src/JKFiskalizatorPOSNET.vbproj -c Release -v q -nologo
exe=src/bin/Release/net48/JK_Fiskalizator_POSNET.exe
if [ -n "$DISPLAY" ]; then exec mono "$exe"; else exec xvfb-run -a mono "$exe"; fi

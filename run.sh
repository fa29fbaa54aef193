#!/bin/bash
# Builds and starts the program against the local database stand-in: FrmImportar, or the screen
# named by the argument (FrmImportar_B or FrmParametros_B). Without a screen it runs under Xvfb,
# with openbox as its window manager (Mono's SendKeys, which moves on with Enter, needs one).
set -e
cd "$(dirname "$0")"
dotnet build src/ImportarCTBCALVITOR.vbproj -nologo -v q
bash stubs/mariadb.sh
export LANG=pt_PT.UTF-8
PROGRAMA=src/bin/Debug/net48/ImportarCTBCALVITOR.exe
if [ -n "$DISPLAY" ]; then mono "$PROGRAMA" "$@"; else xvfb-run -a -s "-screen 0 1600x900x24" sh -c 'openbox & exec mono "$@"' sh "$PROGRAMA" "$@"; fi

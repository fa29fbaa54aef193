#!/bin/bash
# Builds and runs the tests: starts the database stand-in with a database of the tests' own
# (calvitor_testes) and runs them under Xvfb, with openbox as the window manager that Mono's
# SendKeys needs, and with the Portuguese culture the program assumes.
set -e
cd "$(dirname "$0")/.."
bash stubs/mariadb.sh calvitor_testes
export LANG=pt_PT.UTF-8
xvfb-run -a -s "-screen 0 1600x900x24" sh -c 'openbox & exec dotnet test "$@"' sh tests/ImportarCTBCALVITOR.Tests.vbproj "$@"

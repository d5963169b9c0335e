#!/usr/bin/env bash
# Builds the program, the stand-in and the tests, then runs the tests under Xvfb against the
# stand-in on a fresh data folder. Ends with a line "N passed, N failed".
set -e
cd "$(dirname "$0")/.."
dotnet build stubs -nologo -v q
dotnet build tests -nologo -v q
datos=$(mktemp -d)
consola=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
set +e
xvfb-run -a bash stubs/con-servidor.sh "$datos" mono "$consola" tests/bin/Debug/net48/PruebasExistencias.dll -parallel none | tee "$datos/salida.txt"
resultado=${PIPESTATUS[0]}
set -e
resumen=$(grep -o "Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*" "$datos/salida.txt" | tail -1)
total=$(echo "$resumen" | sed -E 's/Total: ([0-9]+).*/\1/')
fallidas=$(echo "$resumen" | sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+)/\1+\2/')
echo "$((total - fallidas)) passed, $((fallidas)) failed"
exit $resultado

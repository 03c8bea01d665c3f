#!/bin/bash
# Installs what is missing, loads the stand-in databases anew, builds, and runs the tests under
# Mono and Xvfb with a registry of their own.
set -e
cd "$(dirname "$0")/.."
pakiety="mono-devel libmono-system-windows-forms4.0-cil libgdiplus xvfb xauth mariadb-server postgresql"
dpkg -s $pakiety >/dev/null 2>&1 || { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $pakiety >/dev/null; }
bash stubs/bazy.sh
dotnet build -v q -nologo tests >/dev/null
HOME_TESTOW=$(mktemp -d)
wynik=$(mktemp)
HOME=$HOME_TESTOW MONO_IOMAP=all xvfb-run -a -s "-screen 0 1024x768x24" mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Debug/net48/JKPresta2OPT.Tests.dll | tee $wynik && kod=0 || kod=$?
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' $wynik | awk -F'[ ,]+' '{print $2-$6 " passed, " $6+$4 " failed"}'
exit $kod

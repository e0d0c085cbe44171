#!/usr/bin/env bash
# Installs what is missing, builds every project and runs every test under Mono and Xvfb.
set -eu
cd "$(dirname "$0")"
./install.sh
dotnet build CYVETOCodeAuditor.slnx
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
export MONO_IOMAP=all
status=0
for tests in 001_CYVETOCodeAuditor/src/UnitTests/bin/Debug/net48/CYVETO.CodeAuditor.UnitTests.dll \
	003_CaldeVan/CaldeVanTests/bin/Debug/net48/CaldeVanTests.dll; do
	(cd "$(dirname "$tests")" && xvfb-run -a mono "$runner" "$(basename "$tests")" --noresult) || status=1
done
exit $status

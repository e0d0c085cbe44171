#!/usr/bin/env bash
# Installs what is missing, builds every project and runs every test under Mono and Xvfb.
set -eu -o pipefail
cd "$(dirname "$0")"
./install.sh
# The mail server stand-in, unless something answers on 127.0.0.1:25 already.
stubs/smtp
dotnet build CYVETOCodeAuditor.slnx
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
export MONO_IOMAP=all
status=0
log="$(mktemp)"
for tests in 001_CYVETOCodeAuditor/src/UnitTests/bin/Debug/net48/CYVETO.CodeAuditor.UnitTests.dll \
	003_CaldeVan/CaldeVanTests/bin/Debug/net48/CaldeVanTests.dll; do
	(cd "$(dirname "$tests")" && xvfb-run -a mono "$runner" "$(basename "$tests")" --noresult) | tee -a "$log" || status=1
done
# One closing line over both runners' counts.
awk -F'[:,] *' '/Test Count:/ {p += $4; f += $6} END {print p " passed, " f " failed"}' "$log"
rm -f "$log"
exit $status

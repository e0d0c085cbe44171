#!/usr/bin/env bash
# Installs what is missing, builds, and starts the program (under Xvfb when there is no display).
set -eu
cd "$(dirname "$0")"
root="$PWD"
./install.sh
# The mail server stand-in, unless something answers on 127.0.0.1:25 already.
stubs/smtp
dotnet build 001_CYVETOCodeAuditor/src/CYVETO.CodeAuditor.csproj >&2
export PATH="$root/stubs/bin:$PATH"
export MONO_IOMAP=all
cd 001_CYVETOCodeAuditor/src/bin/Debug/net48
if [ -z "${DISPLAY:-}" ]; then
	exec xvfb-run -a mono CYVETO.CodeAuditor.exe "$@"
fi
exec mono CYVETO.CodeAuditor.exe "$@"

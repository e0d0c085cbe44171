#!/usr/bin/env bash
# Installs, from Debian's packages, what the build, the tests and the program need and this machine lacks.
set -eu
need=()
for p in mono-complete xvfb xauth sqlite3 tidy python3-aiosmtpd xsltproc; do
	dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
	apt-get update
	DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi

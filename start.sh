#!/usr/bin/env bash
# Starts MIRELIA with what it needs: installs what is missing (Mono, Xvfb, MariaDB, poppler-utils,
# the fonts the reports use, the SMTP sink and Azurite), builds the solution, starts MariaDB, the
# SQL Server stand-in, the SMTP sink and Azurite (hosts/start.sh), loads
# the database when it is not there yet, and runs the program (under Xvfb when there is no display).
# With --install-only it stops after the installs (.ci/run uses that).
set -euo pipefail
cd "$(dirname "$0")"
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
command -v mariadbd >/dev/null || need+=(mariadb-server mariadb-client)
command -v pdftotext >/dev/null || need+=(poppler-utils)
[ -d /usr/share/fonts/truetype/dejavu ] || need+=(fonts-dejavu-core)
[ -d /usr/lib/python3/dist-packages/aiosmtpd ] || need+=(python3-aiosmtpd)
command -v npm >/dev/null || need+=(nodejs npm)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi
# Azurite's blob service for the backup jobs (3.35 is the last release that runs on Node before 21).
command -v azurite-blob >/dev/null || npm install -g azurite@3.35.0
[ "${1:-}" = --install-only ] && exit 0

dotnet build MIRELIA.sln -nologo -v q
bash stubs/SqlServer/start.sh
bash hosts/start.sh
bash stubs/Outlook/start.sh
mariadb -e 'USE MIRELIA' 2>/dev/null || bash 001_MIRELIACommonDAL/Database/load.sh
export MONO_IOMAP=all
# The program is written for a UK business (postcodes, counties, VAT numbers): pounds and UK dates.
export LANG=en_GB.UTF-8
if [ -n "${DISPLAY:-}" ]; then
  mono 002_MIRELIAMainScreens/src/bin/Debug/net48/MIRELIA.exe
else
  xvfb-run -a mono 002_MIRELIAMainScreens/src/bin/Debug/net48/MIRELIA.exe
fi

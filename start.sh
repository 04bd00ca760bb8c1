#!/usr/bin/env bash
# Starts MIRELIA with what it needs: installs what is missing (Mono, Xvfb, MariaDB, poppler-utils,
# the fonts the reports use), builds the solution, starts MariaDB and the SQL Server stand-in, loads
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
if [ ${#need[@]} -gt 0 ]; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi
[ "${1:-}" = --install-only ] && exit 0

dotnet build MIRELIA.sln -nologo -v q
bash stubs/SqlServer/start.sh
bash stubs/Outlook/start.sh
mariadb -e 'USE MIRELIA' 2>/dev/null || bash 001_MIRELIACommonDAL/Database/load.sh
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
  mono 002_MIRELIAMainScreens/src/bin/Debug/net48/MIRELIA.exe
else
  xvfb-run -a mono 002_MIRELIAMainScreens/src/bin/Debug/net48/MIRELIA.exe
fi

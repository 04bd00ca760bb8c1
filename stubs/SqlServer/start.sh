#!/usr/bin/env bash
# Stand-in for SQL Server: starts MariaDB when it is not running, then the TDS listener
# (SqlServerStandIn.exe, run with mono) in the background, and waits until its port answers.
# Usage: stubs/SqlServer/start.sh [path to SqlServerStandIn.exe]
# Without a path it takes the build output: $MIRELIA_OBJ/SqlServer/bin/Debug/net48 when
# MIRELIA_OBJ is set, else stubs/SqlServer/bin/Debug/net48. The listener's output goes to
# $SQLSERVER_STANDIN_LOG (default /tmp/sqlserver-standin.log).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
exe=${1:-${MIRELIA_OBJ:+$MIRELIA_OBJ/SqlServer/bin/Debug/net48/SqlServerStandIn.exe}}
exe=${exe:-$here/bin/Debug/net48/SqlServerStandIn.exe}
log=${SQLSERVER_STANDIN_LOG:-/tmp/sqlserver-standin.log}
[ -f "$exe" ] || { echo "start.sh: $exe not found; build stubs/SqlServer/SqlServer.vbproj first" >&2; exit 1; }

setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" "$exe.config"; }
addr=$(setting ListenAddress); port=$(setting ListenPort)
dbhost=$(setting MariaDbHost); dbport=$(setting MariaDbPort)
answers() { (exec 3<>"/dev/tcp/$1/$2") 2>/dev/null; }
wait_for() { for _ in $(seq 60); do answers "$1" "$2" && return 0; sleep 0.5; done; return 1; }

if ! answers "$dbhost" "$dbport"; then
  service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
  wait_for "$dbhost" "$dbport" || { echo "start.sh: MariaDB does not answer on $dbhost:$dbport" >&2; exit 1; }
fi

if answers "$addr" "$port"; then
  echo "SQL Server stand-in already answers on $addr:$port"
  exit 0
fi
nohup mono "$exe" >"$log" 2>&1 &
pid=$!
wait_for "$addr" "$port" || { echo "start.sh: the stand-in did not start, see $log" >&2; exit 1; }
echo "SQL Server stand-in (pid $pid) answers on $addr:$port, MariaDB on $dbhost:$dbport; log: $log"

#!/usr/bin/env bash
# Creates the MIRELIA database from nothing on the local MariaDB: drops and recreates the
# database, loads the area files in order and creates the administrator's MariaDB account
# {APPNAMESPACE}_{UserName} with EXECUTE on the database
# and the rights SecurityHelper needs to manage the app users' logins. Run as a MariaDB administrator
# (root through the local socket). Settings (environment variables, with their defaults):
#   MIRELIA_DATABASE        MIRELIA    the database
#   MIRELIA_APPNAMESPACE    MIRELIA    the application namespace of the program's settings
#   MIRELIA_ADMIN_USER      Admin      the administrator's user name in the program
#   MIRELIA_ADMIN_PASSWORD  Mirelia1!  the administrator's first password
#   MIRELIA_MYSQL           mariadb    the client command (and its connection options)
set -euo pipefail
cd "$(dirname "$0")"
db=${MIRELIA_DATABASE:-MIRELIA}
ns=${MIRELIA_APPNAMESPACE:-MIRELIA}
user=${MIRELIA_ADMIN_USER:-Admin}
password=${MIRELIA_ADMIN_PASSWORD:-Mirelia1!}
mysql=${MIRELIA_MYSQL:-mariadb}

# Start MariaDB when it is not running.
$mysql -e 'SELECT 1' >/dev/null 2>&1 || service mariadb start >/dev/null

q() { sed -e 's/\\/\\\\/g' -e "s/'/''/g" <<<"$1"; }   # a value as the inside of an SQL string literal
$mysql -e "DROP DATABASE IF EXISTS \`$db\`; CREATE DATABASE \`$db\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;"
for f in [0-9][0-9]_*.sql; do
  $mysql "$db" < "$f" || { echo "load.sh: $f failed" >&2; exit 1; }
done

account="$(q "${ns}_${user}")"
$mysql "$db" <<SQL
UPDATE Config SET AppNamespace = '$(q "$ns")';
UPDATE DBUser SET UserName = '$(q "$user")' WHERE DBUserID = 1;
CREATE USER IF NOT EXISTS '$account'@'%';
ALTER USER '$account'@'%' IDENTIFIED BY '$(q "$password")';
GRANT EXECUTE ON \`$db\`.* TO '$account'@'%' WITH GRANT OPTION;
-- SecurityHelper creates and drops the app users' logins and reads them back, as a SQL Server
-- security administrator would.
GRANT CREATE USER ON *.* TO '$account'@'%';
GRANT SELECT ON mysql.global_priv TO '$account'@'%';
GRANT SELECT ON mysql.db TO '$account'@'%';
GRANT SELECT ON mysql.user TO '$account'@'%';
-- The backup (usp_Admin_ProcessDatabaseBackup, mariadb-dump behind the SQL Server stand-in) reads
-- the whole database as a SQL Server backup operator would.
GRANT SELECT, SHOW VIEW, TRIGGER, LOCK TABLES ON \`$db\`.* TO '$account'@'%';
GRANT SELECT ON mysql.proc TO '$account'@'%';
SQL
echo "Database $db loaded; administrator login: ${ns}_${user} (user name $user)"

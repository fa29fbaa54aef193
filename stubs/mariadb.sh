#!/bin/bash
# Stand-in for the program's SQL Server database: Debian's MariaDB, on 127.0.0.1:3306 with a data
# folder of its own outside the repository. Starts it when it is not running, then makes the
# database and the user named by the first argument (calvitor, as src/App.config names; the
# password is the name) and loads src/schema.sql into it when that database is new.
set -e
BASE=${1:-calvitor}
DADOS=${CALVITOR_MARIADB:-/var/tmp/calvitor-mariadb}
ESQUEMA="$(cd "$(dirname "$0")/.." && pwd)/src/schema.sql"
SQL="mariadb --socket=$DADOS/mariadb.sock -u$(id -un)"

if ! $SQL -e "SELECT 1" >/dev/null 2>&1; then
  if [ ! -d "$DADOS/mysql" ]; then
    mkdir -p "$DADOS"
    mariadb-install-db --user="$(id -un)" --datadir="$DADOS" --lower-case-table-names=1 >"$DADOS/instalar.log" 2>&1
  fi
  mariadbd --user="$(id -un)" --datadir="$DADOS" --socket="$DADOS/mariadb.sock" --pid-file="$DADOS/mariadb.pid" \
    --bind-address=127.0.0.1 --port=3306 --lower-case-table-names=1 --skip-name-resolve --log-error="$DADOS/erros.log" >/dev/null 2>&1 &
  for i in $(seq 60); do $SQL -e "SELECT 1" >/dev/null 2>&1 && break; sleep 0.5; done
fi

if [ -z "$($SQL -N -e "SHOW DATABASES LIKE '$BASE'")" ]; then
  $SQL -e "CREATE DATABASE $BASE; CREATE USER IF NOT EXISTS '$BASE'@'%' IDENTIFIED BY '$BASE';
           GRANT ALL ON $BASE.* TO '$BASE'@'%';"
  $SQL "$BASE" <"$ESQUEMA"
fi

#!/usr/bin/env bash
# Arranca MariaDB para la librería (en 127.0.0.1:$SELLARIO_PUERTO o 3306, datos en $SELLARIO_BD o /tmp/sellario-bd),
# crea la base samm con su usuario y carga schema.sql. "iniciarBD.sh detener" lo para por su PID.
set -e
DATA=${SELLARIO_BD:-/tmp/sellario-bd}
PUERTO=${SELLARIO_PUERTO:-3306}
if [ "$1" = "detener" ]; then
  [ -f "$DATA/mariadbd.pid" ] && kill "$(cat "$DATA/mariadbd.pid")" && echo "MariaDB detenido"
  exit 0
fi
command -v mariadbd >/dev/null || { apt-get update -q &&
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q mariadb-server mariadb-client; }
[ -f "$DATA/mariadbd.pid" ] && kill "$(cat "$DATA/mariadbd.pid")" 2>/dev/null && sleep 1
rm -rf "$DATA"; mkdir -p "$DATA" /run/mysqld; chown mysql:mysql "$DATA" /run/mysqld
mariadb-install-db --no-defaults --user=mysql --datadir="$DATA/data" \
  --auth-root-authentication-method=normal --lower-case-table-names=1 --skip-test-db >"$DATA/install.log" 2>&1
mariadbd --no-defaults --user=mysql --datadir="$DATA/data" --socket="$DATA/mysqld.sock" \
  --port="$PUERTO" --bind-address=127.0.0.1 --pid-file="$DATA/mariadbd.pid" --log-error="$DATA/error.log" \
  --lower-case-table-names=1 --character-set-server=utf8mb4 --collation-server=utf8mb4_uca1400_spanish_as_ci \
  --sql-mode=MSSQL,NO_BACKSLASH_ESCAPES,STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_ENGINE_SUBSTITUTION \
  --tmpdir="$DATA" --max-recursive-iterations=100 --skip-log-bin >/dev/null 2>&1 &
for i in $(seq 100); do mariadb-admin --socket="$DATA/mysqld.sock" -uroot ping >/dev/null 2>&1 && break; sleep 0.1; done
mariadb --socket="$DATA/mysqld.sock" -uroot -e "CREATE DATABASE samm;
  CREATE USER 'samm'@'127.0.0.1' IDENTIFIED BY 'samm'; GRANT ALL ON samm.* TO 'samm'@'127.0.0.1';
  CREATE USER 'samm'@'localhost' IDENTIFIED BY 'samm'; GRANT ALL ON samm.* TO 'samm'@'localhost';"
mariadb --socket="$DATA/mysqld.sock" -uroot samm < "$(dirname "$0")/schema.sql"
echo "MariaDB listo en 127.0.0.1:$PUERTO (base samm, PID $(cat "$DATA/mariadbd.pid"))"

#!/usr/bin/env bash
# Runs the site on this machine (installs nothing; see README.md for the packages).
#   bash run.sh start   MariaDB, fresh database from db/, build src/, fastcgi-mono-server4 + nginx
#   bash run.sh test    the same, then builds and runs tests/ and stops the site again
#   bash run.sh stop    stops fastcgi-mono-server4 and nginx (MariaDB keeps running)
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
RUN=/tmp/shopinventory-run
SITE=http://127.0.0.1:8088
OPEN="$SITE/stubs/Login.aspx?ReturnUrl=%2fInventory%2fDocumentTemplate.aspx%3fLangID%3d1%26StaffID%3d2%26StaffRoleID%3d1%26InvenID%3d1"

fail() { echo "run.sh: $*" >&2; exit 1; }

stop_site() {
  local name pid i
  for name in nginx fastcgi; do
    [ -f "$RUN/$name.pid" ] || continue
    pid=$(cat "$RUN/$name.pid"); rm -f "$RUN/$name.pid"
    # only a process of ours: a stale pid file may name some other process by now
    tr '\0' ' ' 2>/dev/null <"/proc/$pid/cmdline" | grep -q "$RUN\|fastcgi-mono-server4.*$ROOT" || continue
    kill "$pid" 2>/dev/null || continue
    for i in $(seq 20); do kill -0 "$pid" 2>/dev/null || break; sleep 0.5; done
    kill -9 "$pid" 2>/dev/null || true
  done
}

start_db() {
  [ -f db/schema.sql ] || fail "db/schema.sql is missing"
  [ -f db/data.sql ] || fail "db/data.sql is missing"
  if ! mysqladmin ping >/dev/null 2>&1; then
    if [ -x /etc/init.d/mariadb ] && command -v service >/dev/null; then
      service mariadb start >/dev/null
    else
      (mysqld_safe >"$RUN/mysqld.log" 2>&1 &)
    fi
  fi
  local i
  for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
  mysqladmin ping >/dev/null 2>&1 || fail "MariaDB does not answer"
  mysql <<'SQL'
DROP DATABASE IF EXISTS shopinventory;
CREATE DATABASE shopinventory CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE OR REPLACE USER 'shopweb'@'127.0.0.1' IDENTIFIED BY 'shopweb';
CREATE OR REPLACE USER 'shopweb'@'localhost' IDENTIFIED BY 'shopweb';
GRANT ALL PRIVILEGES ON shopinventory.* TO 'shopweb'@'127.0.0.1';
GRANT ALL PRIVILEGES ON shopinventory.* TO 'shopweb'@'localhost';
SQL
  mysql --default-character-set=utf8mb4 shopinventory <db/schema.sql || fail "loading db/schema.sql failed"
  mysql --default-character-set=utf8mb4 shopinventory <db/data.sql || fail "loading db/data.sql failed"
  echo "database shopinventory loaded from db/schema.sql and db/data.sql"
}

start_site() {
  mkdir -p "$RUN/nginx-temp"
  stop_site
  start_db
  (cd src && dotnet build -nologo -v:q) || fail "building src failed"
  cat >"$RUN/nginx.conf" <<EOF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/nginx-temp/body;
  proxy_temp_path $RUN/nginx-temp/proxy;
  fastcgi_temp_path $RUN/nginx-temp/fastcgi;
  uwsgi_temp_path $RUN/nginx-temp/uwsgi;
  scgi_temp_path $RUN/nginx-temp/scgi;
  server {
    listen 127.0.0.1:8088;
    charset utf-8;
    root $ROOT/src;
    location / {
      fastcgi_pass 127.0.0.1:9088;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
EOF
  MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9088 \
    >"$RUN/fastcgi.log" 2>&1 </dev/null &
  echo $! >"$RUN/fastcgi.pid"
  nginx -p "$RUN" -e "$RUN/nginx-error.log" -c "$RUN/nginx.conf" || { stop_site; fail "nginx did not start"; }
  echo "waiting for the site (the first request compiles it) ..."
  local i code=000
  for i in $(seq 60); do
    code=$(curl -s -o /dev/null -w '%{http_code}' --max-time 90 "$SITE/stubs/Login.aspx" || true)
    case "$code" in 2??|3??) break ;; esac
    sleep 2
  done
  case "$code" in
    2??|3??) ;;
    *) tail -n 30 "$RUN/fastcgi.log" "$RUN/nginx-error.log" >&2 || true
       stop_site; fail "the site does not answer (last HTTP status $code); logs in $RUN" ;;
  esac
}

run_tests() {
  start_site
  trap stop_site EXIT
  dotnet build tests -nologo -v:q || fail "building tests failed"
  local pkgs runner rc=0 attrs total failed skipped
  pkgs=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
  runner="${pkgs%/}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
  [ -f "$runner" ] || fail "xunit console runner not found at $runner"
  rm -f "$RUN/results.xml"
  mono "$runner" tests/bin/Tests.dll -noshadow -parallel none -xml "$RUN/results.xml" || rc=$?
  [ -f "$RUN/results.xml" ] || { echo "run.sh: the runner wrote no results" >&2; exit $(( rc ? rc : 1 )); }
  attrs=$(grep -o '<assembly [^>]*>' "$RUN/results.xml" | head -n 1)
  total=$(echo "$attrs" | sed -n 's/.* total="\([0-9]*\)".*/\1/p')
  failed=$(echo "$attrs" | sed -n 's/.* failed="\([0-9]*\)".*/\1/p')
  skipped=$(echo "$attrs" | sed -n 's/.* skipped="\([0-9]*\)".*/\1/p')
  echo "$(( ${total:-0} - ${failed:-0} - ${skipped:-0} )) passed, ${failed:-0} failed, ${skipped:-0} skipped"
  [ "${total:-0}" -gt 0 ] || { echo "run.sh: no test ran" >&2; rc=1; }
  exit "$rc"
}

case "${1:-}" in
  start) start_site
         echo "The site runs. Open: $OPEN"
         echo "Stop it with: bash run.sh stop" ;;
  test)  run_tests ;;
  stop)  stop_site; echo "site stopped" ;;
  *)     echo "usage: bash run.sh start|test|stop" >&2; exit 2 ;;
esac

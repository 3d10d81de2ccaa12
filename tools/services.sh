# Shared by ./start and ./test: installs what is missing, builds every part and starts the
# services the two applications need. Everything run-time lives in .run/ (git-ignored).
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/.run
export MONO_IOMAP=all
export PATH=$ROOT/stubs:$PATH
PIDS=()

install_missing() {
  local need=()
  command -v mono >/dev/null || need+=(mono-complete)
  command -v fastcgi-mono-server4 >/dev/null || need+=(mono-fastcgi-server4)
  command -v nginx >/dev/null || need+=(nginx-light)
  command -v mariadbd >/dev/null || need+=(mariadb-server)
  /usr/bin/python3 -c 'import aiosmtpd' 2>/dev/null || need+=(python3-aiosmtpd)
  if [ ${#need[@]} -gt 0 ]; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
  fi
}

build() {
  for p in GalraRen/src/GalraRen.vbproj Tournamant/src/Tournamant.csproj \
           stubs/SqlServer/SqlServer.csproj; do
    [ -f "$ROOT/$p" ] || continue
    dotnet build -nologo -v q -c Release "$ROOT/$p" >"$ROOT/.build.log" 2>&1 \
      || { grep -E "error" "$ROOT/.build.log" | sort -u >&2; return 1; }
  done
  return 0
}

wait_port() { # port name
  for _ in $(seq 1 100); do
    (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null && return 0
    sleep 0.2
  done
  echo "$2 did not start on port $1" >&2; return 1
}

start_background() { # name command...
  local name=$1; shift
  "$@" >"$RUN/$name.log" 2>&1 &
  PIDS+=($!)
}

start_database() { # fresh|keep
  local data=$RUN/mariadb
  [ "$1" = fresh ] && rm -rf "$data"
  local new=0
  if [ ! -d "$data/mysql" ]; then
    mkdir -p "$data"
    mariadb-install-db --no-defaults --datadir="$data" --user=root --lower-case-table-names=1 \
      --auth-root-authentication-method=normal >"$RUN/mariadb-install.log" 2>&1 || return 1
    new=1
  fi
  start_background mariadb mariadbd --no-defaults --datadir="$data" --user=root \
    --socket="$RUN/mysqld.sock" --port=3306 --bind-address=127.0.0.1 --lower-case-table-names=1 \
    --sql-mode=NO_BACKSLASH_ESCAPES,NO_ENGINE_SUBSTITUTION --character-set-server=utf8mb4 \
    --collation-server=utf8mb4_general_ci --skip-log-bin
  wait_port 3306 MariaDB || return 1
  if [ $new = 1 ]; then
    load_schema galraren "$ROOT"/GalraRen/db/*.sql || return 1
    load_schema tourny "$ROOT"/Tournamant/db/*.sql || return 1
  fi
}

load_schema() { # database files...
  local db=$1; shift
  mariadb --socket="$RUN/mysqld.sock" -uroot -e "CREATE DATABASE IF NOT EXISTS $db"
  for f in "$@"; do
    [ -f "$f" ] || continue
    mariadb --socket="$RUN/mysqld.sock" -uroot "$db" <"$f" || { echo "loading $f failed" >&2; return 1; }
  done
}

start_services() { # fresh|keep
  # The editor's file manager (EasyWebEditor) works in Uploads/, which holds only what users upload.
  mkdir -p "$RUN" "$ROOT/GalraRen/src/Uploads"
  start_database "$1" || return 1
  if [ -f "$ROOT/stubs/SqlServer/SqlServer.csproj" ]; then
    start_background sqlserver dotnet "$ROOT/stubs/SqlServer/bin/Release/net10.0/SqlServer.dll"
    wait_port 1433 "SQL Server stand-in" || return 1
  fi
  start_background smtp /usr/bin/python3 -u -m aiosmtpd -n -l 127.0.0.1:25
  wait_port 25 "mail sink" || return 1
  start_background fastcgi fastcgi-mono-server4 --socket=tcp:127.0.0.1:9000 \
    --applications=/:"$ROOT/GalraRen/src/",/Tourny:"$ROOT/Tournamant/src/"
  wait_port 9000 fastcgi-mono-server4 || return 1
  sed "s|@RUN@|$RUN|g" "$ROOT/tools/nginx.conf" >"$RUN/nginx.conf"
  start_background nginx nginx -c "$RUN/nginx.conf" -g 'daemon off;'
  wait_port 8080 nginx || return 1
}

stop_services() {
  for p in "${PIDS[@]}"; do kill "$p" 2>/dev/null; done
  wait 2>/dev/null
}

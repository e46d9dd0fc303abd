#!/usr/bin/env bash
# ./run.sh test   installs what is missing (apt, NuGet), builds everything and runs all tests
#                 against a site and database of their own (port 8081, database privelix_test).
# ./run.sh start  starts MariaDB and serves the site on http://127.0.0.1:8080 until stopped.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
site=$root/DalrariaPrivelix/src
tests=$root/DalrariaPrivelix/tests
export PATH="$root/stubs:$PATH"

install() {
    local need="" p
    for p in mono-complete mono-fastcgi-server4 nginx-light libgdiplus mariadb-server; do
        dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
    done
    if [ -n "$need" ]; then
        apt-get update -q
        DEBIAN_FRONTEND=noninteractive apt-get install -y -q $need
    fi
}

database() {
    mariadb-admin ping >/dev/null 2>&1 || service mariadb start || (mysqld_safe >/dev/null 2>&1 &)
    for _ in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
    local host
    for host in 127.0.0.1 localhost; do
        mariadb -e "CREATE USER IF NOT EXISTS 'privelix'@'$host' IDENTIFIED BY 'privelix';
                    GRANT ALL ON \`privelix%\`.* TO 'privelix'@'$host';"
    done
}

# serve SITE PORT FASTCGI_PORT WORK_DIR: fastcgi-mono-server4 behind nginx, in the background.
serve() {
    mkdir -p "$4"
    sed "s#@DIR@#$4#g; s#@ROOT@#$1#; s#@PORT@#$2#; s#@FASTCGI@#$3#" "$root/stubs/nginx.conf" > "$4/nginx.conf"
    (cd "$1" && exec fastcgi-mono-server4 /applications=/:"$1" /socket=tcp:127.0.0.1:"$3") > "$4/mono.log" 2>&1 &
    nginx -c "$4/nginx.conf" &
    for _ in $(seq 180); do
        case $(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$2/") in 000|502) sleep 1 ;; *) return 0 ;; esac
    done
    echo "the site on port $2 did not start; see $4/mono.log" >&2
    return 1
}

install
dotnet build "$tests" -nologo -v q
database
case "${1:-}" in
test)
    work=/tmp/privelix-test
    rm -rf "$work" && mkdir -p "$work"
    cp -r "$site" "$work/site"
    sed -i 's/Database=privelix;/Database=privelix_test;/' "$work/site/Web.config"
    mariadb -e 'DROP DATABASE IF EXISTS privelix_test'
    trap 'kill $(jobs -p) 2>/dev/null' EXIT
    serve "$work/site" 8081 9001 "$work"
    mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe" \
        "$tests/bin/Debug/net48/DalrariaPrivelix.Tests.dll"
    ;;
start)
    trap 'kill $(jobs -p) 2>/dev/null' EXIT
    serve "$site" 8080 9000 /tmp/privelix
    echo "serving http://127.0.0.1:8080/ (Ctrl+C stops)"
    wait
    ;;
*)
    echo "usage: ./run.sh test|start" >&2
    exit 2
    ;;
esac

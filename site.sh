#!/bin/bash
# Builds the application and serves it on 127.0.0.1 (Debian's nginx-light in front of fastcgi-mono-server4).
#   ./site.sh start   builds, starts the site on port $PORT (8080 by default), prints each page's address; Ctrl-C stops it
#   ./site.sh test    builds, starts the site on its own port ($TEST_PORT, 8089 by default), runs all the tests, stops it
cd "$(dirname "$0")"
ROOT=$(pwd)
PROJECTS="stubs/SqlServerStandIn/SqlServerStandIn.csproj App.vbproj Web.csproj"
TESTS="tests/MasterTests/MasterTests.vbproj tests/WebTests/WebTests.csproj"
PAGES="stubs/Login.aspx TurnoDataGrelha.aspx pontopessoal.aspx HorariosPessoalDataVigor.aspx"

build() {
    for p in "$@"; do dotnet build "$p" -nologo -v q -clp:ErrorsOnly || exit 1; done
}

serve() { # port
    local dir="$ROOT/obj/site-$1"
    stop "$1"
    mkdir -p "$dir/tmp" "$ROOT/App_Data"
    cat > "$dir/nginx.conf" <<CONF
pid $dir/nginx.pid;
error_log $dir/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $dir/tmp; fastcgi_temp_path $dir/tmp; proxy_temp_path $dir/tmp;
    uwsgi_temp_path $dir/tmp; scgi_temp_path $dir/tmp;
    server {
        listen 127.0.0.1:$1;
        root $ROOT;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$(($1 + 1000));
        }
    }
}
CONF
    fastcgi-mono-server4 /applications=/:"$ROOT" /socket=tcp:127.0.0.1:$(($1 + 1000)) > "$dir/fastcgi.log" 2>&1 &
    echo $! > "$dir/fastcgi.pid"
    nginx -p "$dir" -c "$dir/nginx.conf" || exit 1
    for i in $(seq 1 120); do
        curl -s -o /dev/null -f "http://127.0.0.1:$1/stubs/Login.aspx" && return 0
        sleep 1
    done
    echo "the site did not start: see $dir" >&2; exit 1
}

stop() { # port
    local dir="$ROOT/obj/site-$1"
    [ -f "$dir/nginx.pid" ] && nginx -p "$dir" -c "$dir/nginx.conf" -s stop 2>/dev/null
    [ -f "$dir/fastcgi.pid" ] && kill "$(cat "$dir/fastcgi.pid")" 2>/dev/null
    rm -f "$dir/nginx.pid" "$dir/fastcgi.pid"
}

case "$1" in
start)
    PORT=${PORT:-8080}
    build $PROJECTS
    serve "$PORT"
    trap 'stop $PORT; exit 0' INT TERM
    for p in $PAGES; do echo "http://127.0.0.1:$PORT/$p"; done
    echo "Ctrl-C stops the site."
    while true; do sleep 3600; done
    ;;
test)
    PORT=${TEST_PORT:-8089}
    build $PROJECTS $TESTS
    serve "$PORT"
    RUNNER="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
    SITE_URL="http://127.0.0.1:$PORT/" SITE_ROOT="$ROOT" mono "$RUNNER" \
        tests/MasterTests/bin/MasterTests.dll tests/WebTests/bin/WebTests.dll -noshadow -parallel none -xml obj/tests.xml
    stop "$PORT"
    python3 - <<'PY'
import xml.etree.ElementTree as ET
a = ET.parse("obj/tests.xml").getroot().findall("assembly")
passed = sum(int(x.get("passed")) for x in a); failed = sum(int(x.get("failed")) + int(x.get("errors", 0)) for x in a)
print(f"{passed} passed, {failed} failed")
raise SystemExit(1 if failed or not passed else 0)
PY
    ;;
*)
    echo "usage: $0 start|test"; exit 2
    ;;
esac

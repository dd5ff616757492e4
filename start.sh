#!/usr/bin/env bash
# Builds the site and serves it on http://127.0.0.1:${PORT:-8080}/PP/PaymentHistory.aspx; test.sh uses its functions.
set -e
cd "$(dirname "$0")"

setup() { # installs what the site and its callers ($@) need, then builds it
    local packages="mono-fastcgi-server4 libmono-system-web-extensions4.0-cil libmono-sqlite4.0-cil nginx-light sqlite3 curl $*"
    dpkg -s $packages >/dev/null 2>&1 || { apt-get update && apt-get install -y $packages; }
    npm ci --no-audit --no-fund
    mkdir -p src/jqueryui/js src/PP/js
    cp node_modules/jquery/jquery.js src/jqueryui/js/jquery-1.9.0.js
    cp node_modules/jquery-ui-dist/jquery-ui.js src/PP/js/jquery-ui-1.10.0.custom.js
    cp node_modules/jquery-ui-dist/jquery-ui.css src/PP/CSS/jquery-ui-1.10.0.custom.css
    cp -r node_modules/jquery-ui-dist/images src/PP/CSS/
    dotnet build src/App.vbproj
}

serve() { # serves folder $1 on 127.0.0.1:$2 until the script ends, with nginx's files in folder $3
    mkdir -p "$3"
    sed "s|SITE|$1|; s/WEBPORT/$2/; s/APPPORT/$(($2 + 1))/" nginx.conf > "$3/nginx.conf"
    cp /etc/nginx/fastcgi_params "$3"
    PATH="$PWD/src/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$1" /socket=tcp:127.0.0.1:$(($2 + 1)) > "$3/mono.log" 2>&1 &
    nginx -p "$3" -c nginx.conf
    trap "nginx -p '$3' -c nginx.conf -s stop 2>/dev/null; kill $!" EXIT
    for i in $(seq 60); do curl -sf -o /dev/null "http://127.0.0.1:$2/stubs/SignIn.aspx" && break; sleep 1; done
}

[ "$0" = "$BASH_SOURCE" ] || return 0
setup
[ -f src/App_Data/portal.db ] || sqlite3 src/App_Data/portal.db < src/App_Data/schema.sql
serve "$PWD/src" "${PORT:-8080}" "$PWD/.run"
echo "Serving http://127.0.0.1:${PORT:-8080}/PP/PaymentHistory.aspx; Ctrl-C stops it."
wait

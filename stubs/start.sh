#!/usr/bin/env bash
# Starts AmtsVersionUp (built with `dotnet build src`) under Mono on the current display, with
# stand-ins for what it reaches outside itself:
# - the download site: nginx serves SITE (which holds archives/FILE) for any host name, reached
#   through http_proxy; a file SITE lacks answers 404. It stops when the program ends.
# - the Windows folder: windir is stubs/windows, which holds Microsoft.NET/Framework/v4.0.30319/vbc.exe.
# Usage: bash stubs/start.sh SITE
set -eu
here=$(cd "$(dirname "$0")" && pwd)
site=$(cd "$1" && pwd)
port=18080
prefix=$(mktemp -d)
cat > "$prefix/nginx.conf" <<CONF
master_process off; daemon off; pid nginx.pid; error_log stderr;
events {}
http { access_log off; server { listen 127.0.0.1:$port; root "$site"; } }
CONF
nginx -p "$prefix" -c "$prefix/nginx.conf" -e stderr &
trap 'kill $!; rm -rf "$prefix"' EXIT
for i in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.1; done
windir="$here/windows" http_proxy="http://127.0.0.1:$port" MONO_IOMAP=all \
  mono "$here/../src/bin/Debug/net48/AmtsVersionUp.exe"

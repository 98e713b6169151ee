#!/usr/bin/env bash
# Starts ZenbeLor as a user runs it here: builds it and the stand-in web service into out/, brings
# up what it needs (stubs/entorno.sh), starts the stand-in web service on 127.0.0.1:PORT (data in
# out/datos), points ZenbeLor.ini's URL keys at it when they are missing, then runs the program.
# Usage: ./start.sh [PORT]   (8765 by default)
set -euo pipefail
cd "$(dirname "$0")"
port=${1:-8765}
dotnet build -nologo -v q src/ZenbeLor.vbproj -o out/ZenbeLor
dotnet build -nologo -v q stubs/servidor/Servidor.vbproj -o out/servidor
. stubs/entorno.sh
mono out/servidor/Servidor.exe "$port" out/datos > out/servidor.log 2>&1 &
servidor=$!
trap 'kill $servidor 2>/dev/null' EXIT
ini=out/ZenbeLor/ZenbeLor.ini
url=http://127.0.0.1:$port/api
[ -f "$ini" ] || echo "[Definicion]" > "$ini"
grep -q '^URLT=' "$ini" || printf 'URLC=%s/sector/\nURLT=%s/ticket/\nURLR=%s/comercio/\nURLIns=%s/comercio/@@@?cuotaactiva=0\n' "$url" "$url" "$url" "$url" >> "$ini"
cd out/ZenbeLor
mono ZenbeLor.exe

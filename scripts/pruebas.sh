#!/usr/bin/env bash
# Builds everything and runs the tests: builds src/sammcomponentes.vbproj and tests/pruebas.vbproj, starts the site in
# the background on a free port (scripts/iniciar.sh, a fresh src/App_Data/samm.db), runs the xunit
# console runner under Mono from tests/, stops the site and exits with the runner's code.
# The tests get SAMM_URL (the site's address); tests/App.config points them at src/App_Data/samm.db.
set -uo pipefail
raiz=$(cd "$(dirname "$0")/.." && pwd)
cd "$raiz"

dotnet build src/sammcomponentes.vbproj -nologo -v q || exit 1
dotnet build tests/pruebas.vbproj -nologo -v q || exit 1
paquetes=${NUGET_PACKAGES:-$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')}
runner=$paquetes/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
[ -f "$runner" ] || { echo "pruebas.sh: no $runner (tests/pruebas.vbproj restores xunit.runner.console 2.9.3)"; exit 1; }

puerto=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
tmp=$(mktemp -d /tmp/samm-pruebas.XXXXXX)
PUERTO=$puerto SAMM_SIN_COMPILAR=1 bash scripts/iniciar.sh > "$tmp/sitio.log" 2>&1 &
sitio=$!
parar() { kill -TERM "$sitio" 2>/dev/null; wait "$sitio" 2>/dev/null; }
trap 'parar; rm -rf "$tmp"' EXIT
trap 'exit 130' INT TERM

for _ in $(seq 1 180); do
  grep -q '^Site:' "$tmp/sitio.log" && break
  kill -0 "$sitio" 2>/dev/null || break
  sleep 1
done
if ! grep -q '^Site:' "$tmp/sitio.log"; then
  echo "pruebas.sh: the site did not start:"; cat "$tmp/sitio.log"; exit 1
fi

export SAMM_URL=http://127.0.0.1:$puerto MONO_IOMAP=all
(cd tests && mono "$runner" bin/pruebas.dll -xml "$tmp/resultado.xml")
codigo=$?
if [ -f "$tmp/resultado.xml" ]; then
  python3 - "$tmp/resultado.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"pruebas: {a.get('passed')} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed, {a.get('skipped')} skipped")
PY
fi
if [ "$codigo" != 0 ]; then echo "--- site log ---"; tail -n 60 "$tmp/sitio.log"; fi
exit "$codigo"

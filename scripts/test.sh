#!/usr/bin/env bash
# Installs what is missing, builds, and runs the tests under Xvfb against a fresh test database.
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$PWD
bash scripts/install.sh
bash scripts/build.sh
PORT=$(grep -o 'Port=[0-9]*' launcher/App.config | cut -d= -f2)
# A server this script starts is stopped again at the end.
if ! mariadb --no-defaults -h127.0.0.1 -P"$PORT" -uroot -e "select 1" >/dev/null 2>&1; then
  trap 'kill "$(cat "$ROOT/.data/mariadb/mysqld.pid")"' EXIT
fi
bash scripts/db.sh poupdtpur_test fresh
export POUPDTPUR_TEST_DB="Server=127.0.0.1;Port=$PORT;Database=poupdtpur_test;Uid=root;Pwd=;SslMode=Disabled;"
export MONO_IOMAP=all
RUNNER=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
cd tests/bin/Debug/net48
rc=0; rm -f results.xml
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$RUNNER" Tests.dll -noshadow -xml "$PWD/results.xml" || rc=$?
python3 - "$PWD/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
exit $rc

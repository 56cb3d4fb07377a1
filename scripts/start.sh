#!/usr/bin/env bash
# Opens the form as the main program would: bash scripts/start.sh [PUR|PRT] [document no]
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/install.sh
bash scripts/build.sh
bash scripts/db.sh poupdtpur sample
MONO_IOMAP=all exec mono launcher/bin/Debug/net48/Launcher.exe "$@"

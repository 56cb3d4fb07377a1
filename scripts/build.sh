#!/usr/bin/env bash
# Builds the form library, the Crystal Reports stand-in, the launcher and the tests.
set -euo pipefail
cd "$(dirname "$0")/.."
export NUGET_CERT_REVOCATION_MODE=offline DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
dotnet build launcher/Launcher.vbproj -nologo -v q
dotnet build tests/Tests.vbproj -nologo -v q

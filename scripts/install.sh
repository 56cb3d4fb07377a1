#!/usr/bin/env bash
# Installs what the build, the start and the tests need and the machine lacks (Debian packages).
set -euo pipefail
if ! command -v mono >/dev/null || ! command -v mariadbd >/dev/null || ! command -v xvfb-run >/dev/null \
   || [ ! -f /usr/lib/mono/4.5/Facades/System.Runtime.dll ] || [ ! -d /usr/lib/mono/gac/System.Xml.Linq ]; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -qq
  # mono-devel brings the facade assemblies and System.Xml.Linq that the xunit runner loads.
  apt-get install -y -qq mono-runtime libmono-system-windows-forms4.0-cil mono-devel libmono-system-xml-linq4.0-cil \
    mariadb-server xvfb xauth >/dev/null
fi

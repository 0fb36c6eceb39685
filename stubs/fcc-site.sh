#!/usr/bin/env bash
# Stand-in for the FCC download site, which can't be reached here: zips the sample HD.dat,
# AM.dat and EN.dat beside this script (made-up records in the FCC layout) into l_amat.zip and
# serves it over HTTP on 127.0.0.1, by default at http://127.0.0.1:8000/l_amat.zip.
# Usage: bash stubs/fcc-site.sh [port]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
site=$(mktemp -d)
cd "$here"
python3 -m zipfile -c "$site/l_amat.zip" HD.dat AM.dat EN.dat
exec python3 -m http.server "${1:-8000}" --bind 127.0.0.1 --directory "$site"

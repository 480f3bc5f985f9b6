#!/bin/bash
# Stand-in for the upgrade server: serves this folder (versions.txt, one "name=version" line a
# product, and the stand-in installer Setup.exe, copied here by the build) on 127.0.0.1.
# Usage: serve.sh [port]; point Tutis at it with the UpgradeServer setting (README).
cd "$(dirname "$0")" && exec python3 -m http.server "${1:-8765}" --bind 127.0.0.1

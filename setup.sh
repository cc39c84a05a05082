#!/usr/bin/env bash
# Installs what a new Debian machine lacks to build, run and test the three programs (as root),
# and points time.windows.com at this machine, where stubs/ntp_standin.py answers.
set -euo pipefail
apt-get update -q
DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete xvfb sqlite3 libsqlite3-0 gcc openssl python3
grep -q '[[:space:]]time\.windows\.com' /etc/hosts || echo '127.0.0.1 time.windows.com' >> /etc/hosts

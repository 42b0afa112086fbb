#!/usr/bin/env bash
# Builds both parts and runs every test. Starts what the tests need on this machine and stops it
# at the end.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
WORK=$(mktemp -d)
PIDS=()
stop() { for pid in "${PIDS[@]}"; do kill "$pid" 2>/dev/null || true; done; wait 2>/dev/null || true; rm -rf "$WORK"; }
trap stop EXIT

# The tests' application data folder (the timer file, updates) is a temporary one.
export XDG_CONFIG_HOME="$WORK/config"

# MariaDB on 127.0.0.1:3211 with the schema that ships with DrateVan and the code's user.
mariadb-install-db --no-defaults --datadir="$WORK/db" --user=root >/dev/null
mariadbd --no-defaults --datadir="$WORK/db" --socket="$WORK/db.sock" --port=3211 \
    --bind-address=127.0.0.1 --user=root >"$WORK/db.log" 2>&1 &
PIDS+=($!)
SQL=(mariadb --no-defaults --socket="$WORK/db.sock" -uroot)
for _ in $(seq 60); do "${SQL[@]}" -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 0.5; done
"${SQL[@]}" < 001_DrateVan/src/Schema.sql
for host in 127.0.0.1 localhost; do
    "${SQL[@]}" -e "CREATE USER 'appuser'@'$host' IDENTIFIED BY 'YOUR_DB_PASSWORD';
        GRANT ALL ON WrestleToolUserInformation.* TO 'appuser'@'$host';
        GRANT ALL ON WrestleToolFileDatabase.* TO 'appuser'@'$host';"
done

# The NTP stand-in on 127.0.0.1:123.
dotnet build 001_DrateVan/stubs/ntp >/dev/null
mono 001_DrateVan/stubs/ntp/bin/Debug/net48/NtpStub.exe &
PIDS+=($!)

# moto's S3 server on 127.0.0.1:4566.
python3 -m moto.server -H 127.0.0.1 -p 4566 >"$WORK/s3.log" 2>&1 &
PIDS+=($!)
for _ in $(seq 60); do (echo >/dev/tcp/127.0.0.1/4566) 2>/dev/null && break; sleep 0.5; done

dotnet build 001_DrateVan/example >/dev/null
dotnet build 002_ObnoDex/example >/dev/null
xvfb-run -a dotnet test 001_DrateVan/tests
xvfb-run -a dotnet test 002_ObnoDex/tests

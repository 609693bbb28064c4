#!/usr/bin/env bash
# Stand-in for the host's SQL server: MariaDB from Debian, its data in .db/ of this checkout, on 127.0.0.1.
# Installs what is missing (mono-complete, mariadb-server), starts the server unless it runs, loads the
# host's tables, the sample rows and the plug-in's procedure, then runs its arguments as a command with
# SHOPAID_DB, the host's connection string, pointing at this server (DB_PORT sets the port, 3307 by default).
set -e
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v mariadbd >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mariadb-server >/dev/null
fi
db=$PWD/.db
port=${DB_PORT:-3307}
if ! mariadb-admin --socket="$db/sock" ping >/dev/null 2>&1; then
  if [ ! -d "$db/data" ]; then
    mkdir -p "$db/data"
    mariadb-install-db --user=root --datadir="$db/data" --auth-root-authentication-method=normal >"$db/log" 2>&1
  fi
  mariadbd --user=root --datadir="$db/data" --socket="$db/sock" --port="$port" --bind-address=127.0.0.1 >>"$db/log" 2>&1 &
  for _ in $(seq 60); do mariadb-admin --socket="$db/sock" ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb --socket="$db/sock" -e 'CREATE DATABASE IF NOT EXISTS shopaid'
cat stubs/shopaid.sql stubs/sample.sql src/ssp_TSMS_GetCustomerDetails.sql | mariadb --socket="$db/sock" shopaid
export SHOPAID_DB=${SHOPAID_DB:-"Server=127.0.0.1;Port=$port;User ID=root;Database=shopaid"}
exec "$@"

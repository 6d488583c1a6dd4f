#!/usr/bin/env bash
# Start of the SQL Server stand-in: PostgreSQL with a fresh database saldo holding stubs/tsql.sql,
# db/schema.sql and then each .sql file named as an argument.
set -euo pipefail
dir=$(dirname "$0")
dpkg -s postgresql >/dev/null 2>&1 || { apt-get update && apt-get install -y postgresql; }
service postgresql start
sql() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 "$@"; }
sql -c "ALTER USER postgres PASSWORD 'postgres'" -c "DROP DATABASE IF EXISTS saldo" -c "CREATE DATABASE saldo"
cat "$dir/tsql.sql" "$dir/../db/schema.sql" "$@" | sql -d saldo

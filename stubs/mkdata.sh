#!/bin/sh
# Makes a solleNex data folder from the schema (solleNex/db) and the sample rows (stubs/sample):
# <folder>/Register.mdb and <folder>/School2024.mdb, SQLite files standing in for the school's Access
# databases, and the placeholder photos in <folder>/LinkedFiles. Running it again rebuilds both databases.
# Usage: stubs/mkdata.sh <folder>
set -e
[ -n "$1" ] || { echo "usage: $0 <folder>" >&2; exit 2; }
here=$(cd "$(dirname "$0")" && pwd)
db="$here/../solleNex/db"
mkdir -p "$1/LinkedFiles"
rm -f "$1/Register.mdb" "$1/School2024.mdb"
# Each job's own sample rows stand in sample/Register-<job>.sql and sample/School-<job>.sql.
rows() { cat "$db/$1.sql" "$here/sample/$1.sql"; for f in "$here/sample/$1"-*.sql; do [ ! -f "$f" ] || cat "$f"; done; }
rows Register | sqlite3 -bail "$1/Register.mdb"
rows School | sqlite3 -bail "$1/School2024.mdb"
cp -R "$here/sample/LinkedFiles/." "$1/LinkedFiles/"

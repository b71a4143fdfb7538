#!/bin/sh
# Creates a Mimerex asset database in the local PostgreSQL from mimerex.sql, as the signed-in user:
#   create-db.sh <dbname> [version]
# version: 111sp1 (the default; tDb.iDbVersion 100 with Version '111sp1', as ExportUtil and
# ImportUtil require) or a number such as 112 (tDb.iDbVersion 112, as
# GenerateNodeRelationshipDiagram requires).
set -e
db=$1
version=${2:-111sp1}
case $version in
    *[!0-9]*) number=100 ;;
    *) number=$version ;;
esac
createdb "$db"
psql -q -X -v ON_ERROR_STOP=1 -d "$db" -f "$(dirname "$0")/mimerex.sql"
psql -q -X -v ON_ERROR_STOP=1 -d "$db" -v number="$number" -v version="$version" <<'SQL'
insert into tDb (iDbVersion, Version, iDbLocaleId) values (:number, :'version', 1033);
SQL

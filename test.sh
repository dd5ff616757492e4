#!/usr/bin/env bash
# Builds the site, serves a copy of it with the tests' seed data on 127.0.0.1:8090, and runs the tests against it and its database.
. "$(dirname "$0")/start.sh"
setup chromium chromium-driver
rm -rf .run/test && mkdir -p .run/test && cp -r src .run/test/site && rm -f .run/test/site/App_Data/*.db
cat src/App_Data/schema.sql tests/seed.sql | sqlite3 .run/test/site/App_Data/portal.db
serve "$PWD/.run/test/site" 8090 "$PWD/.run/test"
SITE_URL=http://127.0.0.1:8090 SITE_DB=$PWD/.run/test/site/App_Data/portal.db dotnet test tests

#!/usr/bin/env bash
# Installs (when missing), initialises and starts PostgreSQL, loads the schema and writes the ODBC DSNs.
# Filled in by the database issue; until then there is nothing to start.
exit 0

#!/bin/bash
# Stops what stubs/start.sh started: the SQL Server stand-in (by the process id it saved) and MariaDB.
pid=$(cat /tmp/sqlserver-standin.pid 2>/dev/null)
if [ -n "$pid" ] && grep -q SqlServerStandIn "/proc/$pid/cmdline" 2>/dev/null; then kill "$pid"; fi
rm -f /tmp/sqlserver-standin.pid
mysqladmin shutdown 2>/dev/null || true

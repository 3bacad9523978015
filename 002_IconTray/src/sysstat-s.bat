#!/bin/sh
# Writes the server statistics beside this script; IconTray reads line 4 (since when).
net statistics server > "$(dirname "$0")/sysstat.txt"

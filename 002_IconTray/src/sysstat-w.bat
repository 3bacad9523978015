#!/bin/sh
# Writes the workstation statistics beside this script; IconTray reads line 4 (since when).
net statistics workstation > "$(dirname "$0")/sysstat.txt"

#!/bin/sh
# Stand-in for the outside program MultiApp (and any program a test starts): records each start
# and its arguments, one line each, in MultiApp.log beside this file.
echo "$*" >> "$(dirname "$0")/MultiApp.log"

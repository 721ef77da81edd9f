#!/bin/sh
# The document opener of the tests (WINHOST_OPEN): keeps a copy of the opened document in $OPENED.
cp "$1" "$OPENED"

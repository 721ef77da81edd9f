#!/bin/sh
# The document opener of the tests (WINHOST_OPEN): records the opened path in $OPENED_LOG.
echo "$1" >> "$OPENED_LOG"

#!/bin/sh
# Test network for the kit (not part of the product): two network namespaces joined by a veth
# pair, set up idempotently. belleto-reader is the reader stand-in's host (10.77.0.1) and
# belleto-app is where the program and the tests run (10.77.0.2), so the broadcast search of
# FormConnect and NetBroadcast never leaves these two hosts.
#
#   stubs/netns.sh [--reader "READER_ARGS"] COMMAND...
#
# runs COMMAND in belleto-app, with READER_NS and READER_IP in its environment; with --reader,
# the reader stand-in (stubs/reader.py READER_ARGS) runs in belleto-reader meanwhile.
set -e
READER_NS=belleto-reader
APP_NS=belleto-app
READER_IP=10.77.0.1
APP_IP=10.77.0.2
export READER_NS READER_IP

if ! ip -n $APP_NS link show bt-app >/dev/null 2>&1 || ! ip -n $READER_NS link show bt-reader >/dev/null 2>&1; then
    ip netns del $APP_NS 2>/dev/null || true
    ip netns del $READER_NS 2>/dev/null || true
    ip netns add $READER_NS
    ip netns add $APP_NS
    ip link add bt-app netns $APP_NS type veth peer name bt-reader netns $READER_NS
    ip -n $READER_NS addr add $READER_IP/24 brd + dev bt-reader
    ip -n $APP_NS addr add $APP_IP/24 brd + dev bt-app
    for ns in $READER_NS $APP_NS; do ip -n $ns link set lo up; done
    ip -n $READER_NS link set bt-reader up
    ip -n $APP_NS link set bt-app up
fi

if [ "$1" = "--reader" ]; then
    # $2 is split into the stand-in's arguments.
    ip netns exec $READER_NS python3 "$(dirname "$0")/reader.py" --host $READER_IP $2 &
    pid=$!
    trap 'kill $pid 2>/dev/null' EXIT INT TERM
    shift 2
    sleep 1
    ip netns exec $APP_NS "$@"
    exit
fi
exec ip netns exec $APP_NS "$@"

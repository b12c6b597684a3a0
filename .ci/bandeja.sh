#!/bin/sh
# The tray host on $DISPLAY: wmdocker, a Window Maker dock app, 24 px icons. It lets a hidden icon
# go and docks it anew, 24x24, when Mono's NotifyIcon shows it again (under trayer a re-docked icon
# now and then kept 1-2 px). With no window manager to place it, the tray window is mapped and put
# at the screen's bottom left here.
wmdocker -iconsize 24 >/dev/null 2>&1 &
w=$(xdotool search --sync --name '^Docker$' | head -1)
alto=$(xdotool getdisplaygeometry | cut -d' ' -f2)
xdotool windowmap "$w" windowmove "$w" 0 $((alto - 26))

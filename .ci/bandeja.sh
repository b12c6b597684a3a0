#!/bin/sh
# The tray host on $DISPLAY: wmdocker, a Window Maker dock app, 24 px icons. It lets a hidden icon
# go and docks it anew, 24x24, when Mono's NotifyIcon shows it again (under trayer a re-docked icon
# now and then kept 1-2 px). With no window manager to place it, the tray window is put at the
# screen's bottom left and mapped here. wmdocker ends on an X error when a window goes while it
# docks it (a program that ends or is killed as its icon shows), and no icon showed after that:
# while the display lasts, a new wmdocker takes its place.
while xdotool getdisplaygeometry >/dev/null 2>&1; do
  wmdocker -iconsize 24 &
  w=$(timeout 10 xdotool search --sync --name '^Docker$' | head -1)
  alto=$(xdotool getdisplaygeometry | cut -d' ' -f2)
  xdotool windowmove "$w" 0 $((alto - 26)) windowmap "$w"
  wait $!
done >/dev/null 2>&1 &
xdotool search --sync --onlyvisible --name '^Docker$' >/dev/null

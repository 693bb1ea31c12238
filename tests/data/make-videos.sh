#!/usr/bin/env bash
# Makes the test videos (GIFs, 20 ms a frame, white background) with ImageMagick 6:
#   two-subjects.gif  80x60, 10 frames: a red 10x10 square moving right along the top and a
#                     blue 12x8 one moving left along the bottom.
#   crossing.gif      80x60, 12 frames: a green 8x8 square moving right across the middle.
#   face.png          40x40: the red 10x10 square of two-subjects.gif alone on white, for enrolment.
set -euo pipefail
cd "$(dirname "$0")"
frames=()
for i in $(seq 0 9); do
	x=$((5 + 5 * i)); b=$((65 - 5 * i))
	frames+=(\( -size 80x60 xc:white -fill red -draw "rectangle $x,8 $((x + 9)),17" -fill blue -draw "rectangle $b,42 $((b + 11)),49" \))
done
convert -delay 2 "${frames[@]}" -loop 0 two-subjects.gif
frames=()
for i in $(seq 0 11); do
	x=$((4 + 6 * i))
	frames+=(\( -size 80x60 xc:white -fill lime -draw "rectangle $x,26 $((x + 7)),33" \))
done
convert -delay 2 "${frames[@]}" -loop 0 crossing.gif
convert -size 40x40 xc:white -fill red -draw "rectangle 15,15 24,24" face.png

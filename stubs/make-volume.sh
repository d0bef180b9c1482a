#!/usr/bin/env bash
# Stand-in for a Windows NTFS volume \\.\N: : makes OUTDIR/N.img, a 16 MiB NTFS image (label
# EVLAREL, 512-byte sectors, 4 KiB clusters) with nested folders, a folder of 71 files (one with a
# 252-character name), a resident file, a fragmented non-resident file and two files deleted
# through the mount, whose contents are kept in OUTDIR/expected/. Built with Debian's ntfs-3g
# (mkntfs, an ntfs-3g FUSE mount); needs root.
# Usage: stubs/make-volume.sh OUTDIR   (re-running replaces what it made in OUTDIR)
set -euo pipefail

out=${1:?usage: make-volume.sh OUTDIR}
mkdir -p "$out"
out=$(cd "$out" && pwd)
img="$out/N.img"
mnt=$(mktemp -d)
cleanup() {
    mountpoint -q "$mnt" && umount "$mnt"
    rmdir "$mnt"
}
trap cleanup EXIT

rm -rf "$img" "$out/expected"
mkdir -p "$out/expected"
truncate -s 16M "$img"
log=$(mkntfs -F -Q -s 512 -c 4096 -L EVLAREL "$img" 2>&1) || { echo "$log" >&2; exit 1; }
ntfs-3g "$img" "$mnt"

mkdir -p "$mnt/Docs/Reports/2009" "$mnt/Many"
printf 'Evlarel NTFS Explorer test volume.\nThis small file stays resident in its MFT record.\n' > "$mnt/Docs/readme.txt"
echo "Annual report 2009" > "$mnt/Docs/Reports/2009/summary.txt"
# A 252-character name: its index entry, longer than a sector, and its MFT record both hold an
# update sequence fixup inside the name.
echo "Board minutes" > "$mnt/Many/Minutes $(seq -s ' ' 1 99 | cut -c1-240).txt"
for i in $(seq -w 1 70); do
    echo "file $i of the Many folder" > "$mnt/Many/file$i.txt"
done
# Appending to two files in turn leaves big.bin in several extents.
for i in $(seq 0 5); do
    seq $((i * 9000 + 1)) $((i * 9000 + 9000)) >> "$mnt/Docs/Reports/big.bin"
    sync
    head -c 8192 /dev/zero | tr '\0' '-' >> "$mnt/Docs/Reports/2008.log"
    sync
done

# Made last and deleted, so their records and clusters stay as they were.
seq -f 'deleted small line %g' 1 9 > "$out/expected/deleted-small.txt"
seq -f 'deleted big line %06g' 1 4500 > "$out/expected/deleted-big.bin"
cp "$out/expected/deleted-small.txt" "$out/expected/deleted-big.bin" "$mnt/"
sync
rm "$mnt/deleted-small.txt" "$mnt/deleted-big.bin"

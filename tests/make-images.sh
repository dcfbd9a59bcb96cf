#!/usr/bin/env bash
# Makes the disk images that the tests read, in the folder given (for NTFSFATREADER_DISKS).
set -euo pipefail
out=$1
mkdir -p "$out"
cd "$out"
rm -f ./*.img
export MTOOLS_SKIP_CHECK=1 MTOOLS_NO_VFAT=1
fill() { head -c "$2" /dev/urandom > "$1"; }
fill PHOTO.JPG 3000; fill SONG.MP3 1536; fill NOTES.TXT 700; fill DATA.BIN 2048; : > EMPTY.TXT
fill REPORT.DOC 5000; fill OLD.ZIP 4096; fill KEEP.PNG 100

# Disk 0: an MBR with a FAT16 partition and an NTFS one; files and a folder deleted on the FAT16.
truncate -s 24M a-mbr.img
printf 'start=2048, size=32768, type=6\nstart=34816, size=8192, type=7\n' | sfdisk -q a-mbr.img
mkfs.fat -F 16 -n MAIN16 --offset 2048 a-mbr.img 16384 > /dev/null 2>&1
printf '\xebR\x90NTFS    ' | dd of=a-mbr.img bs=1 seek=$((34816 * 512)) conv=notrunc status=none
p=a-mbr.img@@1M
mmd -i $p ::DOCS ::DOCS/OLD
mcopy -i $p PHOTO.JPG SONG.MP3 NOTES.TXT DATA.BIN EMPTY.TXT ::
mcopy -i $p REPORT.DOC KEEP.PNG ::DOCS
mcopy -i $p OLD.ZIP ::DOCS/OLD
mdel -i $p ::PHOTO.JPG ::SONG.MP3 ::DATA.BIN ::EMPTY.TXT ::DOCS/REPORT.DOC
mdeltree -i $p ::DOCS/OLD

# Disk 1: a FAT32 volume without a partition table.
truncate -s 34M b-fat32.img
mkfs.fat -F 32 -s 1 -n DISK32 b-fat32.img > /dev/null
mmd -i b-fat32.img ::MEDIA
mcopy -i b-fat32.img SONG.MP3 NOTES.TXT ::MEDIA
mdel -i b-fat32.img ::MEDIA/SONG.MP3

# Disk 2: files in folders, then a quick format.
truncate -s 8M c-formatted.img
mkfs.fat -F 16 -s 1 -n BEFORE c-formatted.img > /dev/null
mmd -i c-formatted.img ::PICS ::PICS/SUB ::MUSIC
mcopy -i c-formatted.img PHOTO.JPG ::PICS
mcopy -i c-formatted.img KEEP.PNG ::PICS/SUB
mcopy -i c-formatted.img SONG.MP3 ::MUSIC
mkfs.fat -F 16 -s 1 -n FORMATTED c-formatted.img > /dev/null

# Disk 3: a FAT12 partition whose table entry was wiped.
truncate -s 4M d-lost.img
printf 'start=2048, size=4096, type=1\n' | sfdisk -q d-lost.img
mkfs.fat -F 12 -n LOST --offset 2048 d-lost.img 2048 > /dev/null 2>&1
mcopy -i d-lost.img@@1M REPORT.DOC ::
mdel -i d-lost.img@@1M ::REPORT.DOC
dd if=/dev/zero of=d-lost.img bs=1 seek=446 count=16 conv=notrunc status=none

# Disk 4: a FAT12 volume whose DIRA/DIRB/LOOP points back at DIRA.
truncate -s 2M e-loop.img
mkfs.fat -F 12 -n LOOP e-loop.img > /dev/null
mmd -i e-loop.img ::DIRA ::DIRA/DIRB ::DIRA/DIRB/LOOP
mcopy -i e-loop.img NOTES.TXT ::DIRA
mdel -i e-loop.img ::DIRA/NOTES.TXT
at() { grep -obUaP "$1" e-loop.img | head -1 | cut -d: -f1; }
dira=$(at 'DIRA {7}\x10')
loop=$(at 'LOOP {7}\x10')
dd if=e-loop.img of=e-loop.img bs=1 skip=$((dira + 26)) seek=$((loop + 26)) count=2 conv=notrunc status=none
rm -f ./*.JPG ./*.MP3 ./*.TXT ./*.BIN ./*.DOC ./*.ZIP ./*.PNG

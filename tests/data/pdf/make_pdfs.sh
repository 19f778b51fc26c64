#!/bin/sh
# Writes the two small test PDFs of the PDF check (CTargetNode.CheckPdf, stubs/DcPDFCk) beside this script:
#   with_outline.pdf  one page, an outline (/Outlines with one entry) and a page thumbnail (/Thumb)
#   no_outline.pdf    one page, no outline and no thumbnail
# Plain text objects, no compression; the xref offsets are counted as the file is written.
set -e
cd "$(dirname "$0")"

# obj N TEXT: appends object N to $out and notes its offset
obj() {
    eval "off_$1=$(wc -c < "$out")"
    printf '%s 0 obj\n%s\nendobj\n' "$1" "$2" >> "$out"
}

# finish N: writes the xref table and trailer for objects 1..N
finish() {
    x=$(wc -c < "$out")
    printf 'xref\n0 %d\n0000000000 65535 f \n' $(($1 + 1)) >> "$out"
    i=1
    while [ $i -le "$1" ]; do
        eval "printf '%010d 00000 n \n' \$off_$i" >> "$out"
        i=$((i + 1))
    done
    printf 'trailer\n<< /Size %d /Root 1 0 R >>\nstartxref\n%d\n%%%%EOF\n' $(($1 + 1)) "$x" >> "$out"
}

content='BT /F1 12 Tf 72 720 Td (Test) Tj ET'
len=$(printf '%s' "$content" | wc -c)

out=with_outline.pdf
printf '%%PDF-1.4\n' > "$out"
obj 1 '<< /Type /Catalog /Pages 2 0 R /Outlines 5 0 R /PageMode /UseOutlines >>'
obj 2 '<< /Type /Pages /Kids [3 0 R] /Count 1 >>'
obj 3 '<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Contents 4 0 R /Resources << /Font << /F1 7 0 R >> >> /Thumb 8 0 R >>'
obj 4 "<< /Length $len >>
stream
$content
endstream"
obj 5 '<< /Type /Outlines /First 6 0 R /Last 6 0 R /Count 1 >>'
obj 6 '<< /Title (Chapter 1) /Parent 5 0 R /Dest [3 0 R /Fit] >>'
obj 7 '<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>'
obj 8 '<< /Width 1 /Height 1 /ColorSpace /DeviceGray /BitsPerComponent 8 /Length 1 >>
stream
x
endstream'
finish 8

out=no_outline.pdf
printf '%%PDF-1.4\n' > "$out"
obj 1 '<< /Type /Catalog /Pages 2 0 R >>'
obj 2 '<< /Type /Pages /Kids [3 0 R] /Count 1 >>'
obj 3 '<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>'
obj 4 "<< /Length $len >>
stream
$content
endstream"
obj 5 '<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>'
finish 5

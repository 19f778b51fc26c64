<?xml version="1.0" encoding="UTF-8"?>
<!-- PHOTO.XML から写真ごとのエントリ（ROOT_INFO / DIR_INFO / FILE_INFO）を作る。写真ファイルは PHOTO\PIC にある。 -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="xml" encoding="UTF-8"/>
	<xsl:template match="/">
		<ROOT_INFO base_tag="photodata">
			<DIR_INFO target="" title="写真一覧" target_tag="写真タイトル" double_click="LEDGER.XSL">
				<xsl:for-each select="/photodata/写真情報">
					<FILE_INFO target_tag="写真ファイル名" id="{position()}" sub_dir="PIC" title="{写真タイトル}"><xsl:value-of select="写真ファイル情報/写真ファイル名"/></FILE_INFO>
				</xsl:for-each>
			</DIR_INFO>
		</ROOT_INFO>
	</xsl:template>
</xsl:stylesheet>

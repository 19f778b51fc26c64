<?xml version="1.0" encoding="UTF-8"?>
<!-- DRAWING.XML から図面一覧のエントリ（ROOT_INFO / DIR_INFO / FILE_INFO）を作る。一覧（DIR_INFO）は台帳のエントリ（double_click に台帳のXSL）。
     target_tag と id は、内容の一覧で何番目のそのタグの行へ移るかを表す。-->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="xml" encoding="UTF-8"/>
	<xsl:template match="/">
		<ROOT_INFO base_tag="drawingdata">
			<DIR_INFO target="" title="図面一覧" target_tag="図面名" double_click="LEDGER.XSL">
				<xsl:for-each select="/drawingdata/図面情報">
					<FILE_INFO target_tag="図面ファイル名" id="{position()}" title="{図面名}"><xsl:value-of select="図面ファイル名"/></FILE_INFO>
				</xsl:for-each>
			</DIR_INFO>
		</ROOT_INFO>
	</xsl:template>
</xsl:stylesheet>

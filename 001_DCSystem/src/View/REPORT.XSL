<?xml version="1.0" encoding="UTF-8"?>
<!-- REPORT.XML から報告書ごとのエントリ（ROOT_INFO / DIR_INFO / FILE_INFO）を作る。
     FILE_INFO の target_tag と id は、一覧表示で何番目の報告書ファイル名の行へ移るかを表す。 -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="xml" encoding="UTF-8"/>
	<xsl:template match="/">
		<ROOT_INFO base_tag="reportdata">
			<DIR_INFO target="" title="報告書一覧" target_tag="報告書名" double_click="LEDGER.XSL">
				<xsl:for-each select="/reportdata/報告書ファイル情報">
					<FILE_INFO target_tag="報告書ファイル名" id="{position()}" title="{報告書名}"><xsl:value-of select="報告書ファイル名"/></FILE_INFO>
				</xsl:for-each>
			</DIR_INFO>
		</ROOT_INFO>
	</xsl:template>
</xsl:stylesheet>

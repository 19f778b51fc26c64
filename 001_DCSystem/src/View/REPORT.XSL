<?xml version="1.0" encoding="UTF-8"?>
<!-- REPORT.XML から報告書一覧のエントリ（ROOT_INFO / DIR_INFO / FILE_INFO）を作る。一覧（DIR_INFO）は台帳のエントリ（double_click に台帳のXSL）。
     target_tag と id は、内容の一覧で何番目のそのタグの行へ移るかを表す。オリジナルファイルは ORG にある。 -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="xml" encoding="UTF-8"/>
	<xsl:template match="/">
		<ROOT_INFO base_tag="reportdata">
			<DIR_INFO target="" title="報告書一覧" target_tag="報告書名" double_click="LEDGER.XSL">
				<xsl:for-each select="/reportdata/報告書ファイル情報">
					<FILE_INFO target_tag="報告書ファイル名" id="{position()}" title="{報告書名}"><xsl:value-of select="報告書ファイル名"/>
						<xsl:for-each select="報告書オリジナルファイル情報/報告書オリジナルファイル名">
							<FILE_INFO target_tag="報告書オリジナルファイル名" id="{count(preceding::報告書オリジナルファイル名) + 1}" sub_dir="ORG"><xsl:value-of select="."/></FILE_INFO>
						</xsl:for-each>
					</FILE_INFO>
				</xsl:for-each>
			</DIR_INFO>
		</ROOT_INFO>
	</xsl:template>
</xsl:stylesheet>

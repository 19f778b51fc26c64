<?xml version="1.0" encoding="UTF-8"?>
<!-- OTHRS.XML からその他一覧のエントリ（ROOT_INFO / DIR_INFO / FILE_INFO）を作る。一覧（DIR_INFO）は台帳のエントリ（double_click に台帳のXSL）。
     target_tag と id は、内容の一覧で何番目のそのタグの行へ移るかを表す。ファイルはサブフォルダ名のフォルダにある。 -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="xml" encoding="UTF-8"/>
	<xsl:template match="/">
		<ROOT_INFO base_tag="othrsdata">
			<DIR_INFO target="" title="その他一覧" target_tag="その他ファイル名" double_click="LEDGER.XSL">
				<xsl:for-each select="/othrsdata/その他情報">
					<FILE_INFO target_tag="その他ファイル名" id="{position()}" sub_dir="{サブフォルダ名}"><xsl:value-of select="その他ファイル名"/></FILE_INFO>
				</xsl:for-each>
			</DIR_INFO>
		</ROOT_INFO>
	</xsl:template>
</xsl:stylesheet>

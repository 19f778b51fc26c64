<?xml version="1.0" encoding="UTF-8"?>
<!-- 台帳（一覧表）：管理ファイルの基礎情報とソフトメーカ用TAG 以外の最上位の要素ごとに BLOCK_INFO を、
     その中の値を持つ要素ごとに ELEM_INFO（title=タグ名、value=値）を作る。同じタグが繰り返すと行が増える。 -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="xml" encoding="UTF-8"/>
	<xsl:template match="/">
		<LEDGER_INFO>
			<xsl:for-each select="/*/*[not(self::基礎情報) and not(self::ソフトメーカ用TAG)]">
				<BLOCK_INFO>
					<xsl:for-each select=".//*[not(*)]">
						<ELEM_INFO title="{name()}" value="{.}"/>
					</xsl:for-each>
				</BLOCK_INFO>
			</xsl:for-each>
		</LEDGER_INFO>
	</xsl:template>
</xsl:stylesheet>

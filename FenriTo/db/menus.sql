-- The menu database of the designer and CalveTra, for SQL Server (T-SQL, one batch).
-- basics holds one row per menu; each menu has a table of its own, named by b_menu, one row
-- per node. The SQL Server stand-in (stubs/SqlServer) builds its database from this script.

CREATE TABLE basics (
    b_id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    b_menu nvarchar(50) NOT NULL,
    b_path nvarchar(255) NULL,
    b_tablebgcolor nvarchar(50) NULL,
    b_altcellbg nvarchar(50) NULL,
    b_tablewidth nvarchar(50) NULL,
    b_cellspacing int NULL,
    b_cellpadding int NULL,
    b_rowheight int NULL,
    b_treespace int NULL,
    b_showimages bit NULL,
    b_imagewidth int NULL,
    b_imageheight int NULL,
    b_plusminus bit NULL,
    b_automenu bit NULL,
    b_autoexpand bit NULL,
    b_querystring nvarchar(255) NULL,
    b_frameset bit NULL,
    b_contentframe nvarchar(50) NULL,
    b_ie_dhtmlmenu bit NULL,
    b_allnodesvisible bit NULL,
    b_reserve bit NULL,
    b_anchor int NULL,
    b_cssfile nvarchar(255) NULL
);

-- The sample menu. A root node has m_parent '0' and its own number as m_child and m_lfd;
-- a child's m_child is its parent's m_child plus "_n", and it keeps its root's m_lfd.
-- m_sort 0 sorts by text. m_ts and m_rh (text size, row height) are 0 unless set: the designer's
-- node form (content.aspx) posts them back as numbers.
CREATE TABLE samplemenu (
    m_id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    m_lfd int NULL,
    m_parent nvarchar(255) NOT NULL,
    m_child nvarchar(255) NOT NULL,
    m_sort int NULL,
    m_text nvarchar(255) NULL,
    m_image nvarchar(255) NULL,
    m_overimage nvarchar(255) NULL,
    m_eximage nvarchar(255) NULL,
    m_url nvarchar(255) NULL,
    m_exurl nvarchar(255) NULL,
    m_target nvarchar(50) NULL,
    m_tooltip nvarchar(255) NULL,
    m_bg nvarchar(50) NULL,
    m_exbg nvarchar(50) NULL,
    m_bgmover nvarchar(50) NULL,
    m_css nvarchar(50) NULL,
    m_urlstring nvarchar(255) NULL,
    m_csstd nvarchar(50) NULL,
    m_indexid nvarchar(50) NULL,
    m_member nvarchar(255) NULL,
    m_ts int NULL DEFAULT 0,
    m_rh int NULL DEFAULT 0
);

INSERT INTO basics (b_menu, b_path, b_tablebgcolor, b_altcellbg, b_tablewidth, b_cellspacing,
    b_cellpadding, b_rowheight, b_treespace, b_showimages, b_imagewidth, b_imageheight,
    b_plusminus, b_automenu, b_autoexpand, b_querystring, b_frameset, b_contentframe,
    b_ie_dhtmlmenu, b_allnodesvisible, b_reserve, b_anchor, b_cssfile)
VALUES ('samplemenu', '/samplemenu', '#FFFFFF', '#EEEEEE', '180', 0,
    2, 20, 16, 1, 16, 16,
    1, 0, 0, '00000', 0, '',
    0, 0, 0, 0, 'default.css');

INSERT INTO samplemenu (m_lfd, m_parent, m_child, m_sort, m_text, m_css) VALUES (1, '0', '1', 0, 'Home', 'default');
INSERT INTO samplemenu (m_lfd, m_parent, m_child, m_sort, m_text, m_css) VALUES (2, '0', '2', 0, 'Products', 'default');
INSERT INTO samplemenu (m_lfd, m_parent, m_child, m_sort, m_text, m_css) VALUES (2, '2', '2_1', 0, 'Product A', 'default');
INSERT INTO samplemenu (m_lfd, m_parent, m_child, m_sort, m_text, m_css) VALUES (2, '2', '2_2', 0, 'Product B', 'default');
INSERT INTO samplemenu (m_lfd, m_parent, m_child, m_sort, m_text, m_css) VALUES (3, '0', '3', 0, 'Contact', 'default');
INSERT INTO samplemenu (m_lfd, m_parent, m_child, m_sort, m_text, m_css) VALUES (3, '3', '3_1', 0, 'Address', 'default');

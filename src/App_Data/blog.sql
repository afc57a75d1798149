CREATE TABLE tblCategories (CategoryID INTEGER PRIMARY KEY, CategoryName TEXT);
CREATE TABLE tblBlog (BlogID INTEGER PRIMARY KEY AUTOINCREMENT, Title TEXT, Description TEXT);
CREATE TABLE tblBlogCatLinks (BlogID INTEGER, CategoryID INTEGER);
INSERT INTO tblCategories VALUES (1, '日記'), (2, '仕事'), (3, '趣味');

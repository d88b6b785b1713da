Imports Open.Disposable
Imports Zalbevio.Remark.Template

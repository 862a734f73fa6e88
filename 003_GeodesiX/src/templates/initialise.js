// Reads the parameters NavigateMap puts on the page's address and loads the maps script, which
// calls initMap (geodesix.js) once it is ready. Included last, so initMap already exists.
var params = new URLSearchParams(location.search);
var query = params.get('q');
(function () {
    var src = (params.get('api') || 'https://maps.googleapis.com/maps/api/js') + '?callback=initMap';
    ['key', 'version', 'language', 'region'].forEach(function (name) {
        var value = params.get(name);
        if (value) src += '&' + (name == 'version' ? 'v' : name) + '=' + encodeURIComponent(value);
    });
    var script = document.createElement('script');
    script.src = src;
    script.async = true;
    document.head.appendChild(script);
})();
